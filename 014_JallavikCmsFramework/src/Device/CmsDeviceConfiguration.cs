using System;
using System.Collections.Generic;
using Jallavik.Cms.Common;
using Jallavik.Cms.Device;
using static Jallavik.Cms.ObjectFactory;

namespace Jallavik.Cms.Framework.Device
{
    /// <summary>
    /// Contains all the methods needed to perform CRUD actions on configured devices
    /// </summary>
    public class CmsDeviceConfiguration : CmsApi<CmsDeviceConfiguration>
    {
        #region Properties
        /// <summary>
        /// Lazily created on first access and cached for this instance.
        /// </summary>
        private ICmsDeviceConfiguration _cmsDeviceConfigurationService = null;

        /// <summary>
        /// Gets the manager for item-specific tasks such as Add, Update, Delete, etc...
        /// </summary>
        protected ICmsDeviceConfiguration CmsDeviceConfigurationService
        {
            get
            {
                if (_cmsDeviceConfigurationService == null)
                {
                    // The cached service is built from RequestInformation on the first read only.
                    return (_cmsDeviceConfigurationService = ObjectFactory.GetDeviceConfiguration(RequestInformation));
                }
                return _cmsDeviceConfigurationService;
            }
        }

        #endregion

        #region Constructors

        /// <summary>
        /// Default constructor for the CmsDeviceConfiguration Class
        /// </summary>
        public CmsDeviceConfiguration()
            : base()
        {
        }

        /// <summary>
        /// Alternative constructor for the CmsDeviceConfiguration Class. Allows for setting the access mode to Administrator
        /// </summary>
        /// <param name="mode"></param>
        public CmsDeviceConfiguration(ApiAccessMode mode) : base(mode) { }

        #endregion

        #region CRUD
        /// <summary>
        /// Adds new Item
        /// </summary>
        /// <param name="deviceType">A CmsDeviceConfigurationData object with the information needed for the creation of a new
        /// Item</param>
        /// <returns>Value of type Int64 containing information for the new Item</returns>
        public long Add(Jallavik.Cms.Device.CmsDeviceConfigurationData deviceType)
        {
            try
            {
                // Returns the long produced by the service; this layer adds nothing to it.
                return CmsDeviceConfigurationService.Add(deviceType);
            }
            catch (Exception ex)
            {
                // Logged here so the failure is recorded even when a caller catches the exception.
                EkException.LogException(ex);
                // Rethrown with the original stack trace intact.
                throw;
            }
        }

        /// <summary>
        /// Updates an existing Item
        /// </summary>
        /// <param name="deviceType">A CmsDeviceConfigurationData object with the information needed for the update of the
        /// Item</param>
        /// <returns>Int64 object value</returns>
        public long Update(CmsDeviceConfigurationData deviceType)
        {
            try
            {
                // Update also returns a long from the service rather than the updated object.
                return CmsDeviceConfigurationService.Update(deviceType);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        /// <summary>
        /// Deletes an existing Item
        /// </summary>
        /// <param name="id">a Long data type that is the Id of the item to delete</param>
        public void Delete(long id)
        {
            try
            {
                // Errors such as an unknown id come from the service and are logged before they
                // are rethrown.
                CmsDeviceConfigurationService.Delete(id);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        /// <summary>
        /// Gets an existing Item
        /// </summary>
        /// <param name="id">a Long data type that is the Id of the item needed</param>
        /// <returns>Returns a CmsDeviceConfigurationData object with the information populated within</returns>
        public CmsDeviceConfigurationData GetItem(long id)
        {
            try
            {
                return CmsDeviceConfigurationService.GetItem(id);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        /// <summary>
        /// Gets a list of Item objects based on a set of sorting and filter criteria
        /// </summary>
        /// <param name="criteria">a CmsDeviceConfigurationCriteria criteria object that contains the sorting and filtering for the query
        /// to retrieve a list of objects</param>
        /// <returns>A list(of CmsDeviceConfigurationData) objects with the array of returned objects</returns>
        public List<CmsDeviceConfigurationData> GetList(Jallavik.Cms.Device.CmsDeviceConfigurationCriteria criteria)
        {
            try
            {
                // The criteria are forwarded untouched.
                return CmsDeviceConfigurationService.GetList(criteria);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        /// <summary>
        /// Reorders a list of device configs based on Ordinal value and the current order of configs in the list.
        /// </summary>
        /// <param name="deviceTypes">list of CmsDeviceConfigurationData objects.</param>
        public void Reorder(List<CmsDeviceConfigurationData> deviceTypes)
        {
            try
            {
                // The list order itself is meaningful: per the summary, the service uses both the
                // Ordinal values and the positions in this list, so callers should not re-sort it
                // before passing it in.
                CmsDeviceConfigurationService.Reorder(deviceTypes);
            }
            catch (Exception ex)
            {
                // Any reorder failure is logged and then rethrown.
                EkException.LogException(ex);
                throw;
            }
        }

        #endregion
    }
}
