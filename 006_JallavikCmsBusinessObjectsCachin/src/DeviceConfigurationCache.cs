using System.Collections.Generic;

using Jallavik.Cms;
using Jallavik.Cms.Device;

namespace Jallavik.Cms.BusinessObjects.Caching
{
    /// <summary>
    /// Jallavik.Cms.BusinessObjects.Caching.DeviceConfigurationCache
    /// </summary>
    public class DeviceConfigurationCache : CacheService<ICmsDeviceConfiguration>, ICmsDeviceConfiguration
    {
        /// <summary>
        /// Initializes a new instance of the DeviceConfigurationCache class.
        /// </summary>
        public DeviceConfigurationCache()
            : base()
        {
        }

        /// <summary>
        /// Initializes a new instance of the DeviceConfigurationCache class.
        /// </summary>
        /// <param name="cacheSeconds">The cache.</param>
        public DeviceConfigurationCache(int cacheSeconds)
            : base(cacheSeconds)
        {
        }

        /// <summary>
        /// Initializes a new instance of the DeviceConfigurationCache class.
        /// </summary>
        /// <param name="cacheSeconds">Amount of seconds until the object expires.</param>
        /// <param name="expirationType">Expiration type for setting cache expiration time.</param>
        public DeviceConfigurationCache(int cacheSeconds, int expirationType)
            : base(cacheSeconds, expirationType)
        {
        }

        /// <summary>
        /// Returns the cache key that will be used to cache the object.
        /// </summary>
        protected override string KeyPrefix
        {
            get
            {
                return "deviceMappingData:";
            }
        }        

        /// <summary>
        /// Returns the device template of the matched configuration
        /// </summary>
        public string GetDeviceTemplate(string url, string deviceModel, string deviceOs, string deviceType)
        {
            // create cache key
            string cacheKeyLookup = this.KeyPrefix + ":URL:" + url + ":MDL:" + deviceModel + ":OS:" + deviceOs + ":TP:" + deviceType;
            
            // check cache for existing object
            string mappingId = base[cacheKeyLookup] as string;

            // The key joins KeyPrefix, which already ends in a colon, with ":URL:", giving
            // "deviceMappingData::URL:...". A null part concatenates as empty, so null and ""
            // share a key. A cached "" is a known empty match; only null from the cache sends the
            // lookup to the service.
            if (mappingId == null)
            {
                // retrieve object from data layer
                mappingId = base.Service.GetDeviceTemplate(url, deviceModel, deviceOs, deviceType);

                // check for empty result, replace with empty string to prevent recache every request
                if (string.IsNullOrEmpty(mappingId)) { mappingId = ""; }
                
                // store data in cache
                CacheItem(cacheKeyLookup, mappingId, new string[] { "Segment:Jallavik" });
            }

            // return object
            return mappingId;
        }

        /// <summary>
        /// Adds a new device configuration to the configurations list.
        /// </summary>
        /// <param name="deviceType">The details of the device config to create</param>
        /// <returns>Returns the newly created configuration id</returns>
        public long Add(CmsDeviceConfigurationData deviceType)
        {
            // Configuration writes do not clear cached template lookups, which are tagged only
            // with "Segment:Jallavik".
            return base.Service.Add(deviceType);
        }

        /// <summary>
        /// Updates the device configuration in the configurations list.
        /// </summary>
        /// <param name="deviceType">The details of the device config to update</param>
        /// <returns>Returns the updated configuration id</returns>
        public long Update(CmsDeviceConfigurationData deviceType)
        {            
            return base.Service.Update(deviceType);
        }

        /// <summary>
        /// Delete a device configuration with the specified Id.
        /// </summary>
        /// <param name="id">The id of the matching device config to delete</param>
        public void Delete(long id)
        {
            base.Service.Delete(id);
        }

        /// <summary>
        /// Retrieves a specific device configuration item
        /// </summary>
        /// <param name="id">The id of the matching device config to retrieve</param>
        public CmsDeviceConfigurationData GetItem(long id)
        {
            // Configuration reads are not cached; only GetDeviceTemplate uses the cache.
            return base.Service.GetItem(id);
        }

        /// <summary>
        /// Returns a list of device configuration items matching the specified criteria
        /// </summary>
        /// <param name="criteria">The criteria to filter the result list</param>
        public List<CmsDeviceConfigurationData> GetList(CmsDeviceConfigurationCriteria criteria)
        {
            return base.Service.GetList(criteria);
        }

        System.Collections.Generic.List<CmsDeviceConfigurationData> ICmsDeviceConfiguration.GetListRef(ref CmsDeviceConfigurationCriteria criteria)
        {
            // criteria is a reference type; the ref is passed on but never reassigned.
            return GetList(criteria);
        }

        /// <summary>
        /// Updates the sort order for the specified device configurations
        /// </summary>
        /// <param name="deviceTypes">Defines the sort order indexes for the matching device configurations</param>
        public void Reorder(List<CmsDeviceConfigurationData> deviceTypes)
        {
            base.Service.Reorder(deviceTypes);
        }
    }
}
