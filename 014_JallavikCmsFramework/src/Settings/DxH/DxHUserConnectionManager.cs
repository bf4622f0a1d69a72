/*
 * Passes add, update, delete, get and list requests for DxH user connection records to an
 * IDxHUserConnection service, which is created from ObjectFactory with this manager's
 * RequestInformation. The service is created on first access and kept in a private field for later
 * calls. Unlike the connection and mapping managers, Add and Update here return nothing, so a
 * caller that needs the saved state must read it back with GetItem or GetList. Any exception is
 * logged through EkException and rethrown.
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
    public class DxHUserConnectionManager : CmsApi<DxHUserConnectionManager>
    {
        #region Constructors

        public DxHUserConnectionManager()
        {
        }

        public DxHUserConnectionManager(ApiAccessMode mode)
            : base(mode)
        {
        }

        #endregion

        #region Properties

        protected IDxHUserConnection DxHUserConnectionDataService
        {
            get
            {
                // The factory runs only while the field is null; after that, the cached instance
                // is returned.
                return _dxhUserConnectionService ?? (_dxhUserConnectionService = ObjectFactory.GetDxHUserConnection(this.RequestInformation));
            }
        }

        private IDxHUserConnection _dxhUserConnectionService;
        #endregion

        public void Add(DxHUserConnectionData dxhUserConnectionData)
        {
            try
            {
                DxHUserConnectionDataService.Add(dxhUserConnectionData);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                // A bare throw keeps the original stack trace after logging.
                throw;
            }
        }

        public void Update(DxHUserConnectionData dxhUserConnectionData)
        {
            try
            {
                DxHUserConnectionDataService.Update(dxhUserConnectionData);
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
                DxHUserConnectionDataService.Delete(id);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        public DxHUserConnectionData GetItem(long id)
        {
            try
            {
                return DxHUserConnectionDataService.GetItem(id);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        /// <summary>
        /// Filtering uses the generic Criteria type keyed by DxHUserConnectionProperty rather than
        /// a dedicated criteria class.
        /// </summary>
        public List<DxHUserConnectionData> GetList(Criteria<DxHUserConnectionProperty> criteria)
        {
            try
            {
                return DxHUserConnectionDataService.GetList(criteria);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }


    }
}
