/*
 * Passes CRUD, list and field queries for smart form configurations through to an
 * ISmartFormConfigurationManager. That service is created on first use from ObjectFactory with
 * this instance's RequestInformation and reused for the life of the instance. Each method logs any
 * exception through EkException.LogException and then rethrows it, so logging never swallows a
 * failure.
 */
using System;
using System.Collections.Generic;
using Jallavik.Cms.Common;
using Jallavik.Cms.Content;
using Jallavik.Cms.Instrumentation;
using Jallavik.Cms.Settings;
using Jallavik.Cms.UrlAliasing;
namespace Jallavik.Cms.Framework.Settings
{
    public class SmartFormConfigurationManager : CmsApi<SmartFormConfigurationManager>
    {
        /// <summary>
        /// Null until SmartFormConfigurationManagerService first reads it.
        /// </summary>
        private ISmartFormConfigurationManager _smartFormConfigurationManagerService;
        #region Constructors
        public SmartFormConfigurationManager() { }
        public SmartFormConfigurationManager(ApiAccessMode mode): base(mode) { }
        #endregion

        #region Properties

        protected ISmartFormConfigurationManager SmartFormConfigurationManagerService
        {
            // The ?? assignment creates the service only while the field is null; without locking,
            // concurrent first reads on a shared instance may each create one.
            get { return _smartFormConfigurationManagerService ?? (_smartFormConfigurationManagerService = ObjectFactory.GetSmartFormConfigurationManager(this.RequestInformation)); }
        }

        #endregion

        #region CRUD

        #region Add

        public SmartFormConfigurationData Add(SmartFormConfigurationData smartFormConfigurationData)
        {
            try
            {
                // The caller's data goes to the service as is, and the service's returned object
                // is handed back.
                return SmartFormConfigurationManagerService.Add(smartFormConfigurationData);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                // A bare throw rethrows the original exception with its stack trace, after it has
                // been logged.
                throw;
            }
        }
        #endregion
        #region Update

        public SmartFormConfigurationData Update(SmartFormConfigurationData smartFormConfigurationData)
        {
            try
            {
                return SmartFormConfigurationManagerService.Update(smartFormConfigurationData);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }
        #endregion
        #region Delete

        public void Delete(long id)
        {
            try
            {
                SmartFormConfigurationManagerService.Delete(id);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }
        #endregion
        #region GetItem

        public SmartFormConfigurationData GetItem(long id)
        {
            try
            {
                return SmartFormConfigurationManagerService.GetItem(id);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }
        #endregion
        #region GetList

        /// <summary>
        /// The criteria object is passed through untouched, so paging and filtering rules are those
        /// of the service.
        /// </summary>
        public List<SmartFormConfigurationData> GetList(SmartFormConfigurationCriteria criteria)
        {
            try
            {
                return SmartFormConfigurationManagerService.GetList(criteria);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }
        #endregion

        #region GetXmlSearchFieldData

        /// <summary>
        /// Returns list of fields for given configuration
        /// </summary>
        /// <param name="id"></param>
        /// <returns></returns>
        public List<SmartFormIndexFieldData> GetXmlSearchFieldData(long id)
        {
            try
            {
                // Same log-and-rethrow wrapper as the CRUD methods around the service's field
                // lookup for one configuration id.
                return SmartFormConfigurationManagerService.GetXmlSearchFieldData(id);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }
        #endregion

        #endregion
    }
}
