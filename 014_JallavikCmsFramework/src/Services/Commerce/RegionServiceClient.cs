namespace Jallavik.Cms.Framework.Services.Commerce
{
    using System.Collections.Generic;
    using Jallavik.Cms.Commerce;
    using Jallavik.Cms.Common;
    using Jallavik.Cms.Framework.Services;
    using Microsoft.Practices.EnterpriseLibrary.Validation;
    using Microsoft.Practices.Unity;

    /// <summary>
    /// This class represents a region service client.
    /// </summary>
    public class RegionServiceClient : ServiceClient<IRegion>, IRegion, ICmsObject
    {
        /// <summary>
        /// Initializes a new instance of the <see cref = "RegionServiceClient" /> class.
        /// </summary>
        [InjectionConstructor]
        public RegionServiceClient()
            : base("Commerce/RegionService.svc")
        {
        }

        /// <summary>
        /// Initializes a new instance of the <see cref = "RegionServiceClient" /> class.
        /// </summary>
        /// <param name = "authenticationToken">Authentication token issued by provider</param>
        public RegionServiceClient(string authenticationToken)
            : base("Commerce/RegionService.svc", authenticationToken)
        {
        }

        /// <summary>
        /// This function adds a new region.
        /// </summary>
        /// <param name="regionData">RegionData object to add.</param>
        /// <returns>Returns an added RegionData object</returns>
        public RegionData Add(RegionData regionData)
        {
            try
            {
                // The region returned by the service is captured before the finally block closes
                // the connection.
                return this.ServiceInstance.Add(regionData);
            }
            finally
            {
                this.CloseService();
            }
        }

        /// <summary>
        /// This function updates an existing region.
        /// </summary>
        /// <param name="regionData">RegionData object to update.</param>
        /// <returns>Returns an updated RegionData object.</returns>
        public RegionData Update(RegionData regionData)
        {
            try
            {
                return this.ServiceInstance.Update(regionData);
            }
            finally
            {
                this.CloseService();
            }
        }

        /// <summary>
        /// This function deletes a region.
        /// </summary>
        /// <param name="regionId">ID of the region to delete</param>
        public void Delete(long regionId)
        {
            try
            {
                // Delete does not call CanDelete first; callers who want that check must run it
                // themselves.
                this.ServiceInstance.Delete(regionId);
            }
            finally
            {
                this.CloseService();
            }
        }

        /// <summary>
        /// This function retrieves a region.
        /// </summary>
        /// <param name="regionId">ID of the region to retrieve</param>
        /// <returns>Selected RegionData object</returns>
        public RegionData GetItem(long regionId)
        {
            try
            {
                return this.ServiceInstance.GetItem(regionId);
            }
            finally
            {
                this.CloseService();
            }
        }

        /// <summary>
        /// This function retrieves a list of regions.
        /// </summary>
        /// <param name="criteria">Only retrieves regions matching criteria.</param>
        /// <returns>A list of regions.</returns>
        List<RegionData> IRegion.GetList(Criteria<RegionProperty> criteria)
        {
            // GetList is implemented explicitly, so it can be called only through an IRegion
            // reference and not on a RegionServiceClient variable.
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
        /// Checks to determine whether a given region can be deleted.
        /// </summary>
        /// <param name="regionId">The region to be checked for deletion effect.</param>
        /// <param name="result">Details regarding what accounts for the inability to
        /// delete the region.</param>
        /// <returns>True if the region can be deleted, else false if there are active
        /// add-ons pending.</returns>
        public bool CanDelete(long regionId, out ValidationResults result)
        {
            try
            {
                // The out result is filled by the remote call; if that call throws, the connection
                // is still closed and the caller gets no result.
                return this.ServiceInstance.CanDelete(regionId, out result);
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
