/*
 * Forwards CRUD and list operations for DxH mapping records to an IDxHMapping service, along with
 * saving, deleting and listing the CMS mappings attached to them. The service is resolved once
 * through the generic ObjectFactory.Get and cached. Request information is set on it afterwards,
 * because the generic lookup takes no request argument. Every public method has the same shape: it
 * calls the service, and on any exception it logs the exception through EkException and rethrows
 * it so the caller still receives the failure.
 */
using System;
using System.Collections.Generic;

using Jallavik.Cms.Settings.DxH;
using Jallavik.Cms.Common;
using static Jallavik.Cms.ObjectFactory;
using System.Web.Services;
using System.Web;

namespace Jallavik.Cms.Framework.Settings.DxH
{
    public class DxHMappingManager : CmsApi<DxHMappingManager>
    {
        /// <summary>
        /// Null until DxHMappingDataService is first read; after that it holds the one service
        /// instance shared by all calls on this manager.
        /// </summary>
        private IDxHMapping _mappingService;

        #region Constructors

        public DxHMappingManager()
        {
        }

        public DxHMappingManager(ApiAccessMode mode)
            : base(mode)
        {
        }
        #endregion

        #region Properties

        protected IDxHMapping DxHMappingDataService
        {
            get
            {
                if( _mappingService == null )
                {
                    // The instance must implement ICmsObject as well as IDxHMapping, or the cast
                    // on the next line throws InvalidCastException; if the factory yields null,
                    // setting RequestInformation throws NullReferenceException.
                    _mappingService = ObjectFactory.Get<IDxHMapping>() as IDxHMapping;
                    ((ICmsObject)_mappingService).RequestInformation = this.RequestInformation;
                }

                return _mappingService;
            }
        }

        #endregion

        public DxHMappingData Add(DxHMappingData dxHMappingData)
        {
            try
            {
                return DxHMappingDataService.Add(dxHMappingData);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                // Rethrowing with a bare throw preserves the original stack trace after logging.
                throw;
            }
        }

        public DxHMappingData Update(DxHMappingData dxHMappingData)
        {
            try
            {
                return DxHMappingDataService.Update(dxHMappingData);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        public void Delete(long id)
        {
            try
            {
                DxHMappingDataService.Delete(id);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        public DxHMappingData GetItem(long id)
        {
            try
            {
                return DxHMappingDataService.GetItem(id);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        public List<DxHMappingData> GetList(DxHMappingCriteria criteria)
        {
            try
            {
                return DxHMappingDataService.GetList(criteria);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        //Saves/Updates the Cms mappings
        public DxHCmsMappingData SaveCmsMappings(DxHCmsMappingData dxhCmsmappingData)
        {
            try
            {
                return DxHMappingDataService.SaveCmsMappings(dxhCmsmappingData);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        //Deletes the cms mapping
        public void DeleteCmsMappings(DxHCmsMappingData dxhCmsmappingData)
        {
            try
            {
                // Returns nothing, so success is signalled only by the absence of an exception.
                DxHMappingDataService.DeleteCmsMappings(dxhCmsmappingData);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        //Gets the cms mappings by Mapping id
        public List<DxHCmsMappingData> GetCmsMappingList(Int64 mapId)
        {
            try
            {
                // Overload resolution picks this form for an Int64 argument and the criteria form
                // for a DxHCmsMappingCriteria; a null literal argument can only match the criteria
                // form, since Int64 is not nullable.
                return DxHMappingDataService.GetCmsMappingList(mapId);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        //Gets the cms mappings by criteria.
        public List<DxHCmsMappingData> GetCmsMappingList(DxHCmsMappingCriteria criteria)
        {
            try
            {
                return DxHMappingDataService.GetCmsMappingList(criteria);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }
    }
}
