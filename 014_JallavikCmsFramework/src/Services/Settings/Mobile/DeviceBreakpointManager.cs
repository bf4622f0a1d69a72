/*
 * Manages device breakpoints by forwarding each call to ServiceInstance, built from the
 * DeviceBreakpointManager.svc name: adding, updating, deleting, fetching one by id and listing by
 * criteria. Each call sits in try/finally, so CloseService runs after it returns or throws, and
 * the client holds no state of its own between calls.
 */
namespace Jallavik.Cms.Framework.Services.Settings.Mobile
{
    using System.Collections.Generic;
    using System.ServiceModel;

    using Jallavik.Cms.Settings.Mobile;

    using Microsoft.Practices.Unity;

    public class DeviceBreakpointManager : ServiceClient<IDeviceBreakpointManager>, IDeviceBreakpointManager
    {
        /// <summary>
        /// Unity builds instances with this constructor; the other constructor passes an
        /// authentication token to the base.
        /// </summary>
        [InjectionConstructor]
        public DeviceBreakpointManager()
            : base("DeviceBreakpointManager.svc")
        {
        }

        public DeviceBreakpointManager(string authenticationToken)
            : base("DeviceBreakpointManager.svc", authenticationToken)
        {
        }

        [OperationContract]
        public DeviceBreakpointData Add(DeviceBreakpointData deviceBreakpointData)
        {
            try
            {
                // Returns the service's object without writing its Id back onto
                // deviceBreakpointData, so callers must read the Id from the returned value.
                return this.ServiceInstance.Add(deviceBreakpointData);
            }
            finally
            {
                this.CloseService();
            }
        }

        [OperationContract]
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

        [OperationContract]
        public DeviceBreakpointData GetItem(long id)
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

        [OperationContract]
        public List<DeviceBreakpointData> GetList(DeviceBreakpointCriteria criteria)
        {
            try
            {
                // The criteria goes through a plain parameter, so no paging total is copied back
                // onto it.
                return this.ServiceInstance.GetList(criteria);
            }
            finally
            {
                this.CloseService();
            }
        }

        [OperationContract]
        public DeviceBreakpointData Update(DeviceBreakpointData deviceBreakpointData)
        {
            try
            {
                return this.ServiceInstance.Update(deviceBreakpointData);
            }
            finally
            {
                this.CloseService();
            }
        }
    }

}
