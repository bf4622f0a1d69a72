/*
 * Exposes add, update, delete, single-item and criteria-based list operations on DxH connection
 * records by forwarding each call to an IDxHConnection service obtained from ObjectFactory. The
 * service is created on first use from this object's RequestInformation and then cached in a
 * field, so later calls on the same manager go to the same instance. Each public method wraps its
 * call so that any exception is logged through EkException and then rethrown unchanged.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;

using Jallavik.Cms.Settings.DxH;
using Jallavik.Cms.Common;
using static Jallavik.Cms.ObjectFactory;
using System.Web.Services;
using System.Web;

namespace Jallavik.Cms.Framework.Settings.DxH
{
    /// <summary>
    /// Code that references this class gets an obsolete-member warning, and Browsable(false) hides
    /// the class from designer property browsers.
    /// </summary>
    [Obsolete]
    [Browsable(false)]
    public class DxHConnectionManager : CmsApi<DxHConnectionManager>
    {
        #region Constructors

        public DxHConnectionManager()
        {
        }

        public DxHConnectionManager(ApiAccessMode mode)
            : base(mode)
        {
        }
        #endregion

        #region Properties

        protected IDxHConnection DxHConnectionDataService
        {
            get
            {
                // The factory is called with RequestInformation only while the field is null, so
                // it runs once per manager after a non-null result is cached.
                return _dxhConnectionService ?? (_dxhConnectionService = ObjectFactory.GetDxHConnection(this.RequestInformation));
            }
        }

        private IDxHConnection _dxhConnectionService;
        #endregion

        public DxHConnectionData Add(DxHConnectionData dxhConnectionData)
        {
            try
            {
                return DxHConnectionDataService.Add(dxhConnectionData);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                // A bare throw keeps the original stack trace, so callers see the service's
                // exception, not one raised here.
                throw;
            }
        }

        public DxHConnectionData Update(DxHConnectionData dxhConnectionData)
        {
            try
            {
                return DxHConnectionDataService.Update(dxhConnectionData);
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
                DxHConnectionDataService.Delete(id);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        public DxHConnectionData GetItem(long id)
        {
            try
            {
                return DxHConnectionDataService.GetItem(id);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        public List<DxHConnectionData> GetList(DxHConnectionCriteria criteria)
        {
            try
            {
                return DxHConnectionDataService.GetList(criteria);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }
    }
}
