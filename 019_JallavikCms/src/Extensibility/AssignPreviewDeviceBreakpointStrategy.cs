/*
 * Keeps each non-template device preview attached to a breakpoint, chosen by comparing the
 * preview's viewport width with breakpoint widths. The add, update and delete hooks each build
 * Criteria filters over previews and load the matches from the preview manager. They then rewrite
 * each preview's BreakpointId and save it with Update before handing control to the base strategy.
 * Neighbouring breakpoints come from single-record width queries through the breakpoint manager.
 * Both managers are fetched from ObjectFactory on first use and kept for the life of the instance.
 */
namespace Jallavik.Cms.Extensibility
{
    using System;
    using Jallavik.Cms.Common;
    using Jallavik.Cms.Settings.Mobile;
    using Jallavik.Cms.Mobile;
    using System.Collections.Generic;
    using System.Linq;

    /// <summary>
    /// This strategy determines the closest breakpoint for a given preview.
    /// </summary>
    public class AssignPreviewDeviceBreakpointStrategy : DeviceBreakpointStrategy
    {
        /// <summary>
        /// The device breakpoint manager.
        /// </summary>
        private IDeviceBreakpointManager breakpoints;

        /// <summary>
        /// The device preview manager.
        /// </summary>
        private IDevicePreviewManager previews;

        /// <summary>
        /// Gets the breakpoint manager instance.
        /// </summary>
        protected IDeviceBreakpointManager Breakpoints
        {
            get
            {
                // The manager is requested from ObjectFactory only while the field is null; later
                // reads reuse the same instance.
                if (this.breakpoints == null)
                {
                    this.breakpoints = ObjectFactory.GetDeviceBreakpointManager();
                }

                return this.breakpoints;
            }
        }

        /// <summary>
        /// Gets the preview manager instance.
        /// </summary>
        protected IDevicePreviewManager Previews
        {
            get
            {
                if (this.previews == null)
                {
                    this.previews = ObjectFactory.GetDevicePreviewManager();
                }

                return this.previews;
            }
        }

        /// <summary>
        /// Ensures that new breakpoints contain the appropriate previews.
        /// </summary>
        /// <param name="breakpoint">The breakpoint that was added.</param>
        public override void OnAfterAddDeviceBreakpoint(DeviceBreakpointData breakpoint)
        {
            // The lower bound of the new breakpoint's range comes from GetPreviousBreakpoint; with
            // no narrower breakpoint the next line falls back to 0.
            DeviceBreakpointData previousBreakpoint = this.GetPreviousBreakpoint(breakpoint);

            int width = previousBreakpoint != null ? previousBreakpoint.Width : default(int);

            var criteria = new Criteria<Jallavik.Cms.Common.DevicePreviewProperty>();
            // Selects non-template previews not already on this breakpoint whose viewport width
            // lies in (width, breakpoint.Width]. Example: with a lower bound of 480, a new 768
            // breakpoint claims previews 481 to 768 wide, and a 480 preview stays where it was.
            criteria.AddFilter(Jallavik.Cms.Common.DevicePreviewProperty.BreakpointId, CriteriaFilterOperator.NotEqualTo, breakpoint.Id);
            criteria.AddFilter(Jallavik.Cms.Common.DevicePreviewProperty.ViewportWidth, CriteriaFilterOperator.GreaterThan, width);
            criteria.AddFilter(Jallavik.Cms.Common.DevicePreviewProperty.ViewportWidth, CriteriaFilterOperator.LessThanOrEqualTo, breakpoint.Width);
            criteria.AddFilter(Jallavik.Cms.Common.DevicePreviewProperty.IsTemplate, CriteriaFilterOperator.EqualTo, 0);

            // Each match is saved one at a time; an empty result writes nothing.
            foreach (var preview in this.Previews.GetList(criteria))
            {
                preview.BreakpointId = breakpoint.Id;
                this.Previews.Update(preview);
            }

            base.OnAfterAddDeviceBreakpoint(breakpoint);
        }

        /// <summary>
        /// Ensures that the breakpoint contains the appropriate devices for its scope.
        /// </summary>
        /// <param name="breakpoint">The breakpoint that was updated.</param>
        public override void OnAfterUpdateDeviceBreakpoint(DeviceBreakpointData breakpoint)
        {
            // Gathers every preview now on this breakpoint, whatever its width or template flag,
            // so that any now outside its range can be moved away.
            var exclusionCriteria = new Criteria<DevicePreviewProperty>();
            exclusionCriteria.AddFilter(DevicePreviewProperty.BreakpointId, CriteriaFilterOperator.EqualTo, breakpoint.Id);

            var excludedPreviews = this.Previews.GetList(exclusionCriteria);

            var criteria = new Criteria<Jallavik.Cms.Common.DevicePreviewProperty>();

            var previousBreakpoint = this.GetPreviousBreakpoint(breakpoint);

            var width = previousBreakpoint != null ? previousBreakpoint.Width : default(int);

            // The second set holds non-template previews on other breakpoints whose width now
            // falls in (previous width, new width]; excluding this id keeps the two sets from
            // overlapping.
            criteria.AddFilter(Jallavik.Cms.Common.DevicePreviewProperty.ViewportWidth, CriteriaFilterOperator.GreaterThan, width);
            criteria.AddFilter(Jallavik.Cms.Common.DevicePreviewProperty.ViewportWidth, CriteriaFilterOperator.LessThanOrEqualTo, breakpoint.Width);
            criteria.AddFilter(Jallavik.Cms.Common.DevicePreviewProperty.BreakpointId, CriteriaFilterOperator.NotEqualTo, breakpoint.Id);
            criteria.AddFilter(Jallavik.Cms.Common.DevicePreviewProperty.IsTemplate, CriteriaFilterOperator.EqualTo, 0);

            // With no wider breakpoint, nextWidth is 0 and the third branch below cannot match a
            // positive width.
            var nextBreakpoint = this.GetNextBreakpoint(breakpoint);

            var nextWidth = nextBreakpoint != null ? nextBreakpoint.Width : default(int);

            excludedPreviews.AddRange(this.Previews.GetList(criteria));

            foreach (var previewDevice in excludedPreviews)
            {
                // Clearing first means a preview that fits no branch ends up at 0. Example:
                // previous 480, this breakpoint now 600, next 1024. A 400 preview moves to the
                // previous breakpoint, 550 stays here, 700 moves to the next, and 1200 is left at
                // 0.
                previewDevice.BreakpointId = 0;
                // The null check matters because width is 0 when there is no previous breakpoint.
                if (previewDevice.ViewportWidth <= width && previousBreakpoint != null)
                {
                    previewDevice.BreakpointId = previousBreakpoint.Id;
                }
                else if (previewDevice.ViewportWidth <= breakpoint.Width)
                {
                    previewDevice.BreakpointId = breakpoint.Id;
                }
                else if (previewDevice.ViewportWidth <= nextWidth)
                {
                    previewDevice.BreakpointId = nextBreakpoint.Id;
                }

                // Every collected preview is saved, even when its BreakpointId ends up unchanged.
                this.Previews.Update(previewDevice);
            }

            base.OnAfterUpdateDeviceBreakpoint(breakpoint);
        }

        /// <summary>
        /// Assigns previews to their old breakpoints based on viewport width.
        /// </summary>
        /// <param name="id">The deleted breakpoint id.</param>
        public override void OnBeforeDeleteDeviceBreakpoint(long id)
        {
            var criteria = new Criteria<Jallavik.Cms.Common.DevicePreviewProperty>();
            // This runs before the delete, so previews still reference this id and can be found.
            criteria.AddFilter(Jallavik.Cms.Common.DevicePreviewProperty.BreakpointId, CriteriaFilterOperator.EqualTo, id);

            var devices = this.Previews.GetList(criteria);

            // An empty list skips Max, which throws on a sequence with no elements.
            if (devices.Count > 0)
            {
                // The widest viewport picks a single target breakpoint, and every preview on the
                // deleted breakpoint moves to it together.
                var vw = devices.Max(p => p.ViewportWidth);

                // Passing id keeps the breakpoint being deleted out of the lookup.
                var previous = this.GetBreakpoint(vw, id);

                // With no candidate, the previews get 0 and are left unassigned.
                var bpId = previous != null ? previous.Id : default(int);

                foreach (var previewDevice in devices)
                {
                    previewDevice.BreakpointId = bpId;
                    this.Previews.Update(previewDevice);
                }
            }

            base.OnBeforeDeleteDeviceBreakpoint(id);
        }

        /// <summary>
        /// Gets the breakpoint closest matching the specified width.
        /// </summary>
        /// <param name="width">The device width.</param>
        /// <param name="excludedBreakpointId">The breakpoint id to exclude.</param>
        /// <returns>The closet breakpoint data.</returns>
        private DeviceBreakpointData GetBreakpoint(int width, long excludedBreakpointId = 0)
        {
            // Queries breakpoints strictly wider than width, sorted by width descending, asking
            // for one record; FirstOrDefault gives null when none qualify.
            var criteria = new DeviceBreakpointCriteria();
            criteria.AddFilter(DeviceBreakpointProperty.Width, CriteriaFilterOperator.GreaterThan, width);
            criteria.OrderByField = DeviceBreakpointProperty.Width;
            criteria.OrderByDirection = Jallavik.Cms.Common.EkEnumeration.OrderByDirection.Descending;
            criteria.PagingInfo.RecordsPerPage = 1;

            // An id of 0 or below adds no exclusion, which is what GetNextBreakpoint gets through
            // the default.
            if (excludedBreakpointId > 0)
            {
                criteria.AddFilter(DeviceBreakpointProperty.Id, CriteriaFilterOperator.NotEqualTo, excludedBreakpointId);
            }

            return this.Breakpoints.GetList(criteria).FirstOrDefault();
        }

        /// <summary>
        /// Retrieves the next breakpoint.
        /// </summary>
        /// <param name="breakpoint">The breakpoint.</param>
        /// <returns>The next breakpoint data, or null.</returns>
        private DeviceBreakpointData GetNextBreakpoint(DeviceBreakpointData breakpoint)
        {
            // Null input raises ArgumentNullException before any query runs.
            if (breakpoint == null)
            {
                throw new ArgumentNullException("breakpoint");
            }

            // No id is excluded here; the breakpoint itself cannot match because the filter needs
            // a width greater than its own.
            return this.GetBreakpoint(breakpoint.Width);
        }

        /// <summary>
        /// Retrieves the previous breakpoint
        /// </summary>
        /// <param name="breakpoint">The breakpoint.</param>
        /// <returns>The previous breakpoint data, or null.</returns>
        private DeviceBreakpointData GetPreviousBreakpoint(DeviceBreakpointData breakpoint)
        {
            var criteria = new DeviceBreakpointCriteria();
            // Queries breakpoints strictly narrower than the given one, sorted by width ascending,
            // asking for one record, and returns the first or null; the strict filter keeps the
            // breakpoint itself out.
            criteria.AddFilter(DeviceBreakpointProperty.Width, CriteriaFilterOperator.LessThan, breakpoint.Width);
            criteria.OrderByField = DeviceBreakpointProperty.Width;
            criteria.OrderByDirection = Jallavik.Cms.Common.EkEnumeration.OrderByDirection.Ascending;
            criteria.PagingInfo.RecordsPerPage = 1;

            return this.Breakpoints.GetList(criteria).FirstOrDefault();
        }
    }
}
