/*
 * Manages device breakpoint records by delegating get, list, add, update and delete to an
 * IDeviceBreakpointManager service. The service is fetched from ObjectFactory with this object's
 * RequestInformation the first time Manager is read, and it is reused afterwards. Each public
 * method logs any exception through EkException and rethrows it, so failures are both recorded and
 * propagated.
 */
using System;
using System.Collections.Generic;
using Jallavik.Cms.Settings.Mobile;
using Jallavik.Cms.Common;
using static Jallavik.Cms.ObjectFactory;
using System.Web.Services;
using System.Web;

namespace Jallavik.Cms.Framework.Settings.Mobile
{
    public class DeviceBreakpointManager : CmsApi<DeviceBreakpointManager>
    {
        /// <summary>
        /// Stays null until Manager is first read.
        /// </summary>
        private IDeviceBreakpointManager _manager;

        #region Constructors

        public DeviceBreakpointManager()
        {
        }

        public DeviceBreakpointManager(ApiAccessMode mode)
            : base(mode)
        {
        }

        #endregion

        #region Properties

        protected IDeviceBreakpointManager Manager
        {
            get
            {
                // The conditional assigns and returns in one expression; when the field is already
                // set, the factory is skipped.
                return _manager == null ? _manager = ObjectFactory.GetDeviceBreakpointManager(RequestInformation) : _manager;
            }
        }
        #endregion

        public DeviceBreakpointData GetItem(long id)
        {
            try
            {
                return Manager.GetItem(id);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                // A bare throw means callers receive the original exception and stack trace.
                throw;
            }
        }

        /// <summary>
        /// The criteria object is passed unchanged, and how null or empty criteria are treated is
        /// left to the service.
        /// </summary>
        public List<DeviceBreakpointData> GetList(DeviceBreakpointCriteria criteria)
        {
            try
            {
                return Manager.GetList(criteria);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        public DeviceBreakpointData Add(DeviceBreakpointData deviceBreakpointData)
        {
            try
            {
                return Manager.Add(deviceBreakpointData);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        public DeviceBreakpointData Update(DeviceBreakpointData deviceBreakpointData)
        {
            try
            {
                return Manager.Update(deviceBreakpointData);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        /// <summary>
        /// Delete a Breakpoint by the given id
        /// </summary>
        public void Delete(long id)
        {
            try
            {
                // Returns nothing, so the only signal of failure is an exception from the service.
                Manager.Delete(id);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }
    }
}
