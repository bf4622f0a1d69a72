namespace Jallavik.Cms.Settings.Mobile
{
    using System;
    using System.Collections.Generic;
    using System.Data.SqlClient;
    using System.ServiceModel;
    using Jallavik.Cms.Common;

    /// <summary>
    /// Represents a TemplateToDeviceGroupManager
    /// </summary>
    [ServiceContract(SessionMode = SessionMode.Allowed)]
    [ServiceKnownType(typeof(TemplateToDeviceGroupData))]
    [ServiceKnownType(typeof(TemplateToDeviceGroupCriteria))]
    public interface ITemplateDeviceGroupManager : ICmsObject
    {
        /// <summary>
        /// Adds new template to Device
        /// </summary>
        /// <param name="templateToBreakpointData">object represents new template item</param>
        /// <returns>TemplateToDeviceGroupData</returns>
        [OperationContract(Action = "Add")]
        TemplateToDeviceGroupData Add(TemplateToDeviceGroupData templateToBreakpointData);

        /// <summary>
        /// Updates an existing device
        /// </summary>
        /// <param name="templateToBreakpointData">object represents Template to Device to update</param>
        /// <returns>TemplateToDeviceGroupData</returns>
        [OperationContract(Action = "Update")]
        TemplateToDeviceGroupData Update(TemplateToDeviceGroupData templateToBreakpointData);

        /// <summary>
        /// Delete Template to Device
        /// </summary>
        /// <param name="templateID">templateID</param>
        /// <param name="BreakpointID">BreakpointID</param>
        [OperationContract(Action = "Delete")]
        void Delete(long templateID, long BreakpointID);

        /// <summary>
        /// Retrieves device by id
        /// </summary>
        /// <param name="templateID">templateID</param>
        /// <param name="BreakpointID">BreakpointID</param>
        /// <returns>TemplateToDeviceGroupData</returns>
        [OperationContract(Action = "GetItem")]
        TemplateToDeviceGroupData GetItem(long templateID, long BreakpointID);

        /// <summary>
        /// Gets devices by criteria
        /// </summary>
        /// <param name="templateToBreakpointCriteria">object represents device criteria</param>
        /// <returns>List of TemplateToDeviceGroupData</returns>
        [OperationContract(Action = "GetList")]
        List<TemplateToDeviceGroupData> GetList(TemplateToDeviceGroupCriteria templateToBreakpointCriteria);


        /// <summary>
        /// Gets devices by criteria
        /// </summary>
        /// <param name="templateToBreakpointCriteria">object represents device criteria</param>
        /// <returns>List of TemplateToDeviceGroupData</returns>
        [OperationContract(Action = "GetListDeviceModelOs")]
        List<TemplateToDeviceGroupData> GetListDeviceModelOs(TemplateToDeviceGroupCriteria templateToBreakpointCriteria);
    }

    /// <summary>
    /// Keys for criteria on template-to-device-group links. Add members only at the end.
    /// </summary>
    public enum TemplateToDeviceGroupProperty
    {
        TemplateId,
        DeviceGroupID,
        TemplateFileName,
        Enabled,
        // Another name callers use for the same property.
        DeviceGroupId = DeviceGroupID
    }
}
