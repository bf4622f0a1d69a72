namespace Jallavik.Cms.Framework.Services.Device
{
    using System.Collections.Generic;

    using Jallavik.Cms.Common;
    using Jallavik.Cms.Device;
    using Jallavik.Cms.Interfaces.Context;

    using Microsoft.Practices.Unity;

    /// <summary>
    /// Contains proxy wrappers that provide a method for each web method that is callable on the CmsDeviceConfigurationService web service.
    /// When the web service is made available as a client WCF web service these wrappers are not needed.
    /// </summary>
    public class CmsDeviceConfigurationServiceClient : ServiceClient<ICmsDeviceConfiguration>, ICmsDeviceConfiguration, ICmsObject
    {
        /// <summary>
        /// Initializes a new instance of the CmsDeviceConfigurationServiceClient class.
        /// </summary>
        [InjectionConstructor]
        public CmsDeviceConfigurationServiceClient()
            : base("CmsDeviceConfigurationService.svc")
        {
        }

        /// <summary>
        /// Initializes a new instance of the CmsDeviceConfigurationServiceClient class.
        /// </summary>
        /// <param name="authenticationToken">The authentication token to use during Api calls.</param>
        public CmsDeviceConfigurationServiceClient(string authenticationToken)
            : base("CmsDeviceConfigurationService.svc", authenticationToken)
        {
        }

        /// <summary>
        /// Adds the specified device type.
        /// </summary>
        /// <param name="deviceType">The device type.</param>
        /// <returns>The value returned by the service for the added device type</returns>
        public long Add(CmsDeviceConfigurationData deviceType)
        {
            try
            {
                // This service returns a long for Add and Update rather than the data object.
                // Nothing is copied back onto deviceType.
                return this.ServiceInstance.Add(deviceType);
            }
            finally
            {
                this.CloseService();
            }
        }

        /// <summary>
        /// Updates the specified device type.
        /// </summary>
        /// <param name="deviceType">The device type.</param>
        /// <returns>The value returned by the service for the updated device type</returns>
        public long Update(CmsDeviceConfigurationData deviceType)
        {
            try
            {
                // The long from the service is returned unchanged. deviceType is not modified
                // here.
                return this.ServiceInstance.Update(deviceType);
            }
            finally
            {
                this.CloseService();
            }
        }

        /// <summary>
        /// Deletes the device type with the specified Id.
        /// </summary>
        /// <param name="id">The id for the device configuration to be deleted</param>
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
        /// Gets a specified device configuration.
        /// </summary>
        /// <param name="id">The unique id for the device configuration.</param>
        /// <returns>A single device configuration instance</returns>
        public CmsDeviceConfigurationData GetItem(long id)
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
        /// Gets a list of all device configurations based on the supplied criteria.
        /// </summary>
        /// <param name="criteria">The Device Configuration Criteria object used to refine the list of device configurations.</param>
        /// <returns>A list of device configurations that met the specified parameters of the criteria.</returns>
        public List<CmsDeviceConfigurationData> GetList(CmsDeviceConfigurationCriteria criteria)
        {
            try
            {
                // The ref call may return a different instance. Only the total record count is
                // copied back onto the caller's criteria.
                CmsDeviceConfigurationCriteria tempCriteria = criteria;
                var list = this.ServiceInstance.GetListRef(ref tempCriteria);
                // Callers that page through device configurations read the total from their own
                // criteria object after this call.
                criteria.PagingInfo.TotalRecords = tempCriteria.PagingInfo.TotalRecords;
                return list;
            }
            finally
            {
                this.CloseService();
            }
        }

        /// <summary>
        /// Gets a list of all device configurations based on the supplied criteria.
        /// </summary>
        /// <param name="criteria">The Device Configuration Criteria object used to refine the list of device configurations.</param>
        /// <returns>A list of device configurations that met the specified parameters of the criteria.</returns>
        List<CmsDeviceConfigurationData> ICmsDeviceConfiguration.GetListRef(ref CmsDeviceConfigurationCriteria criteria)
        {
            // The caller's reference is not replaced. The updated total record count lands on the
            // object it already holds.
            return this.GetList(criteria);
        }

        /// <summary>
        /// Stores the reorder info of device to CMSPositionalConfigurationProperty table
        /// </summary>
        /// <param name="deviceTypes">The list of device configuration data</param>
        public void Reorder(List<CmsDeviceConfigurationData> deviceTypes)
        {
            try
            {
                // The whole list is sent in one call, so the service receives the complete new
                // order at once.
                this.ServiceInstance.Reorder(deviceTypes);
            }
            finally
            {
                this.CloseService();
            }
        }

        /// <summary>
        /// Gets a list of compatible templates based on the supplied url
        /// </summary>
        /// <param name="url">URL for page expected to come back from the IIS Capability Check</param>
        /// <param name="deviceModel">Device model name reported in CMSDeviceConfigurationProperty is used to look into IIS Capability Check XML and checks if the returned page begins with "deviceTemplate|".</param>
        /// <param name="deviceOs">Device os name reported as WURFLosName in CMSDeviceConfigurationProperty</param>
        /// <param name="deviceType">Device type reported as CapabilityName in CMSDeviceConfigurationProperty and a substring of deviceTemplate capability value reported in the IIS Capability Check.</param>
        /// <returns>The template name.</returns>
        public string GetDeviceTemplate(string url, string deviceModel, string deviceOs, string deviceType)
        {
            try
            {
                // All four strings are forwarded unchanged. The template name comes back from the
                // service.
                return this.ServiceInstance.GetDeviceTemplate(url, deviceModel, deviceOs, deviceType);
            }
            finally
            {
                this.CloseService();
            }
        }

        /// <summary>
        /// Gets or sets request information details including performance and auditing.
        /// </summary>
        EkRequestInformation ICmsObject.RequestInformation
        {
            // The ICmsObject property shares its value with the ServiceClient base.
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
