using System.Collections.Generic;
using Jallavik.Cms.Common;
using Jallavik.Cms.Settings;

namespace Jallavik.Cms.BusinessObjects.Settings.Mobile
{
    using DataIO = Jallavik.Cms.Settings.DataIO;
    using Mobile = Jallavik.Cms.Settings.Mobile;

    /// <summary>
    /// Manager for links between templates and device groups. Every call goes to the data layer
    /// with no hooks or validation, unlike the breakpoint manager.
    /// </summary>
    public class TemplateToDeviceGroupManager : CmsBusinessObject, Mobile.ITemplateDeviceGroupManager
    {
        private DataIO.TemplateToDeviceGroupManagerDAL _managerDataIO;
        private DataIO.TemplateToDeviceGroupManagerDAL managerDataIO
        {
            // Created lazily from this object's request information on first access.
            get { return this._managerDataIO ?? (_managerDataIO = new DataIO.TemplateToDeviceGroupManagerDAL(this.RequestInformation)); }
        }

        /// <summary>
        /// Add a breakpoints and templates.
        /// </summary>
        /// <param name="templateToBreakpointData"></param>
        public Mobile.TemplateToDeviceGroupData Add(Mobile.TemplateToDeviceGroupData templateToBreakpointData)
        {
            return this.managerDataIO.Add(templateToBreakpointData);
        }

        /// <summary>
        /// Update a breakpoints and templates.
        /// </summary>
        /// <param name="templateToBreakpointData"></param>
        public Mobile.TemplateToDeviceGroupData Update(Mobile.TemplateToDeviceGroupData templateToBreakpointData)
        {
            return this.managerDataIO.Update(templateToBreakpointData);
        }

        /// <summary>
        /// Delete a breakpoints and templates.
        /// </summary>
        /// <param name="templateID"></param>
        /// <param name="BreakpointID"></param>
        public void Delete(long templateID, long BreakpointID)
        {
            this.managerDataIO.Delete(templateID, BreakpointID);
        }

        /// <summary>
        /// Get breakpoints and templates by template and breakpoint id
        /// </summary>
        /// <param name="templateID"></param>
        /// <param name="BreakpointID"></param>
        /// <returns></returns>
        public Mobile.TemplateToDeviceGroupData GetItem(long templateID, long BreakpointID)
        {
            return this.managerDataIO.GetItem(templateID, BreakpointID);
        }

        /// <summary>
        /// Get breakpoints and templates from criteria
        /// </summary>
        /// <param name="templateToBreakpointCriteria"></param>
        /// <returns></returns>
        public List<Mobile.TemplateToDeviceGroupData> GetList(Mobile.TemplateToDeviceGroupCriteria templateToBreakpointCriteria)
        {
            return this.managerDataIO.GetList(templateToBreakpointCriteria);
        }

        /// <summary>
        /// Get breakpoints and templates from criteria with device groups names
        /// </summary>
        /// <param name="templateToBreakpointCriteria"></param>
        /// <returns></returns>
        public List<Mobile.TemplateToDeviceGroupData> GetListDeviceModelOs(Mobile.TemplateToDeviceGroupCriteria templateToBreakpointCriteria)
        {
            return this.managerDataIO.GetListModelOs(templateToBreakpointCriteria);
        }
    }
}
