using System.Collections.Generic;
using Jallavik.Cms.Settings.Mobile;

namespace Jallavik.Cms.Framework.Settings.Mobile
{
    /// <summary>
    /// Manager for the links between templates and device groups. It forwards every call to the
    /// back-end service unchanged. Unlike most managers here, none of these calls log errors;
    /// exceptions reach the caller unlogged.
    /// </summary>
    public class TemplateToDeviceGroupManager : CmsApi<TemplateToDeviceGroupManager>
    {
        #region Private Members

        /// <summary>
        /// Null until Manager is first read. After that, the same service instance serves this
        /// manager for its whole lifetime.
        /// </summary>
        private ITemplateDeviceGroupManager _TemplateBreakManager;
        /// <summary>
        /// ITemplateDeviceGroupManager object
        /// </summary>
        private ITemplateDeviceGroupManager Manager
        {
            get
            {
                // The service is created on first use, so constructing a manager costs nothing
                // until a call is made.
                if (_TemplateBreakManager == null)
                {
                    // The service is built from this manager's RequestInformation, so it acts in
                    // the caller's request context.
                    _TemplateBreakManager = ObjectFactory.GetTemplateDeviceGroupManager(RequestInformation);
                }
                return _TemplateBreakManager;
            }
        }

        #endregion Private Members


        #region Public API
        /// <summary>
        /// Add a Template to Breakpoint association.
        /// </summary>
        /// <param name="templateToBreakpointData">Template To Breakpoint data</param>
        /// <returns>Newly created Template to Breakpoint data</returns>
        public TemplateToDeviceGroupData Add(TemplateToDeviceGroupData templateToBreakpointData)
        {
            // Returns whatever the service returns for the new association.
            return Manager.Add(templateToBreakpointData);
        }

        /// <summary>
        /// Update a Template to Breakpoint association.
        /// </summary>
        /// <param name="templateToBreakpointData">Template to Breakpoint data</param>
        /// <returns>Updated Template to Breakpoint data</returns>
        public TemplateToDeviceGroupData Update(TemplateToDeviceGroupData templateToBreakpointData)
        {
            return Manager.Update(templateToBreakpointData);
        }

        /// <summary>
        /// Delete a Template to Breakpoint association.
        /// </summary>
        /// <param name="templateID">Template id</param>
        /// <param name="BreakpointID">Breakpoint id</param>
        public void Delete(long templateID, long BreakpointID)
        {
            // An association is identified by the pair of template id and device group id, not by
            // one id alone.
            Manager.Delete(templateID, BreakpointID);
        }

        /// <summary>
        /// Get a Template to Breakpoint association.
        /// </summary>
        /// <param name="templateID">Template id</param>
        /// <param name="BreakpointID">Breakpoint id</param>
        /// <returns>Template to Breakpoint data</returns>
        public TemplateToDeviceGroupData GetItem(long templateID, long BreakpointID)
        {
            // Uses the same two-part key as Delete.
            return Manager.GetItem(templateID, BreakpointID);
        }

        /// <summary>
        /// Get a list of Template to Breakpoint associations.
        /// </summary>
        /// <param name="templateToBreakpointCriteria">Template to Breakpoint Criteria</param>
        /// <returns>List of Template to Breakpoint data</returns>
        public List<TemplateToDeviceGroupData> GetList(TemplateToDeviceGroupCriteria templateToBreakpointCriteria)
        {
            return Manager.GetList(templateToBreakpointCriteria);
        }

        /// <summary>
        /// Get a list of Templates to a Model for a MobileOS .
        /// </summary>
        /// <param name="templateToBreakpointCriteria">Template to Breakpoint Criteria</param>
        /// <returns>List of Template to Breakpoint data</returns>
        public List<TemplateToDeviceGroupData> GetListModelOs(TemplateToDeviceGroupCriteria templateToBreakpointCriteria)
        {
            // This method's name differs from the service method it calls: GetListModelOs calls
            // GetListDeviceModelOs with the same criteria.
            return Manager.GetListDeviceModelOs(templateToBreakpointCriteria);
        }

        #endregion Public API

    }
}
