/*
 * Before and after hooks for adding, updating and deleting device breakpoints. Add and update
 * receive the breakpoint data, while delete receives only its id. None of them takes a
 * CmsEventArgs, so these hooks carry no cancellation flag to pass to CheckCancelAction.
 */
using Jallavik.Cms.Settings.Mobile;

namespace Jallavik.Cms.Extensibility
{
    public abstract class DeviceBreakpointStrategy : StrategyBase
    {
        public virtual void OnAfterAddDeviceBreakpoint(DeviceBreakpointData breakpoint)
        { }

        public virtual void OnAfterDeleteDeviceBreakpoint(long id)
        { }

        public virtual void OnAfterUpdateDeviceBreakpoint(DeviceBreakpointData breakpoint)
        { }

        public virtual void OnBeforeAddDeviceBreakpoint(DeviceBreakpointData breakpoint)
        { }

        public virtual void OnBeforeDeleteDeviceBreakpoint(long id)
        { }

        public virtual void OnBeforeUpdateDeviceBreakpoint(DeviceBreakpointData breakpoint)
        { }

        protected DeviceBreakpointStrategy()
        { }
    }
}
