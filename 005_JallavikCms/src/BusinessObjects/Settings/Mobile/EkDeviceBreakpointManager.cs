/*
 * Manages device breakpoint records and lets pluggable strategies react to changes. Add, Update
 * and Delete each run every loaded strategy's before hook, call the DeviceBreakpointManagerDAL,
 * then run every strategy's after hook. For add and update, the after hooks receive the object the
 * DAL returned rather than the one passed in. GetItem and GetList go straight to the DAL with no
 * hooks. Both the DAL and the strategy list are created on first use and reused for the life of
 * the instance.
 */
using System.Collections.Generic;
using System.Linq;
using Jallavik.Cms.Common;
using Jallavik.Cms.Settings;

namespace Jallavik.Cms.BusinessObjects.Settings.Mobile
{
    using DataIO = Jallavik.Cms.Settings.DataIO;
    using Mobile = Jallavik.Cms.Settings.Mobile;

    public class EkDeviceBreakpointManager : CmsBusinessObject, Mobile.IDeviceBreakpointManager
    {
        private DataIO.DeviceBreakpointManagerDAL _managerDataIO;
        private DataIO.DeviceBreakpointManagerDAL managerDataIO
        {
            // The null-coalescing assignment creates the DAL once with this instance's request
            // information and returns the cached one afterwards.
            get { return this._managerDataIO ?? (_managerDataIO = new DataIO.DeviceBreakpointManagerDAL(this.RequestInformation)); }
        }
        
        #region Strategy

        private List<Jallavik.Cms.Extensibility.DeviceBreakpointStrategy> strategies;
        protected List<Jallavik.Cms.Extensibility.DeviceBreakpointStrategy> Strategies
        {
            get
            {
                if (strategies == null)
                {
                    // Strategies registered under the DeviceBreakpoint name are fetched once and
                    // cached, and they run in list order for every hook.
                    strategies = ObjectFactory.GetStrategyList<Jallavik.Cms.Extensibility.DeviceBreakpointStrategy>("DeviceBreakpoint");
                }
                return strategies;
            }
        }

        #endregion Strategy

        #region Methods

        /// <summary>
        /// Add a breakpoint
        /// </summary>
        /// <param name="deviceBreakpointData"></param>
        public Mobile.DeviceBreakpointData Add(Mobile.DeviceBreakpointData deviceBreakpointData)
        {
            // Strategies get the same object that is then saved, so any change a hook makes to it
            // is what the DAL receives. An exception from a hook stops the call before anything is
            // written.
            this.OnBeforeAddBreakpoint(deviceBreakpointData);
            var result = this.managerDataIO.Add(deviceBreakpointData);
            // Runs only after the DAL returns; if saving throws, no after hooks fire.
            this.OnAfterAddBreakpoint(result);
            return result;
        }

        /// <summary>
        /// Update a breakpoint.
        /// </summary>
        /// <param name="deviceBreakpointData"></param>
        public Mobile.DeviceBreakpointData Update(Mobile.DeviceBreakpointData deviceBreakpointData)
        {
            this.OnBeforeUpdateBreakpoint(deviceBreakpointData);
            var result = this.managerDataIO.Update(deviceBreakpointData);
            this.OnAfterUpdateBreakpoint(result);
            return result;
        }

        /// <summary>
        /// Delete a breakpoint.
        /// </summary>
        /// <param name="id"></param>
        public void Delete(long id)
        {
            // Delete hooks receive only the id, because no record is loaded before or after
            // deleting.
            this.OnBeforeDeleteBreakpoint(id);
            this.managerDataIO.Delete(id);
            this.OnAfterDeleteBreakpoint(id);
        }

        /// <summary>
        /// Get a breakpoint by id
        /// </summary>
        /// <param name="id"></param>
        /// <returns></returns>
        public Mobile.DeviceBreakpointData GetItem(long id)
        {
            return this.managerDataIO.GetItem(id);
        }

        /// <summary>
        /// Get breakpoints from criteria
        /// </summary>
        /// <param name="criteria"></param>
        /// <returns></returns>
        public List<Mobile.DeviceBreakpointData> GetList(Mobile.DeviceBreakpointCriteria criteria)
        {
            return this.managerDataIO.GetList(criteria);
        }

        #endregion Methods

        #region Strategy

        protected void OnAfterAddBreakpoint(Mobile.DeviceBreakpointData breakpoint)
        {
            // An exception from one strategy ends the loop, so later strategies are skipped and
            // the caller sees the exception even though the record is already saved.
            foreach (var strategy in this.Strategies)
            {
                strategy.OnAfterAddDeviceBreakpoint(breakpoint);
            }            
        }

        protected void OnAfterDeleteBreakpoint(long id)
        {
            foreach (var strategy in this.Strategies)
            {
                strategy.OnAfterDeleteDeviceBreakpoint(id);
            }
        }

        protected void OnAfterUpdateBreakpoint(Mobile.DeviceBreakpointData breakpoint)
        {
            foreach (var strategy in this.Strategies)
            {
                strategy.OnAfterUpdateDeviceBreakpoint(breakpoint);
            }
        }

        protected void OnBeforeAddBreakpoint(Mobile.DeviceBreakpointData breakpoint)
        {
            foreach (var strategy in this.Strategies)
            {
                strategy.OnBeforeAddDeviceBreakpoint(breakpoint);
            }
        }

        protected void OnBeforeDeleteBreakpoint(long id)
        {
            foreach (var strategy in this.Strategies)
            {
                strategy.OnBeforeDeleteDeviceBreakpoint(id);
            }
        }

        protected void OnBeforeUpdateBreakpoint(Mobile.DeviceBreakpointData breakpoint)
        {
            foreach (var strategy in this.Strategies)
            {
                strategy.OnBeforeUpdateDeviceBreakpoint(breakpoint);
            }
        }
        #endregion
    }
}
