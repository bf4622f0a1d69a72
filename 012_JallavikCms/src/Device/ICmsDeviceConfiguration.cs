namespace Jallavik.Cms.Device
{
    using System.Collections.Generic;
    using System.ServiceModel;

    using Jallavik.Cms.Common;

    /// <summary>
    /// Device Type Manager Interface
    /// </summary>
    [ServiceContract(SessionMode = SessionMode.Allowed)]
    [ServiceKnownType(typeof(CmsDeviceConfigurationData))]
    [ServiceKnownType(typeof(CmsDeviceConfigurationProperty))]
    [ServiceKnownType(typeof(long[]))]
    public interface ICmsDeviceConfiguration : ICmsObject
    {
        /// <summary>
        /// Adds the specified Device Configuration.
        /// </summary>
        /// <param name="deviceType">Device Type Data.</param>
        /// <returns>The ID of the device configuration.</returns>
        [OperationContract(Action = "Add")]
        long Add(CmsDeviceConfigurationData deviceType);

        /// <summary>
        /// Updates the specified Device Configuration.
        /// </summary>
        /// <param name="deviceType">Device Type Data.</param>
        /// <returns>The ID of the device configuration.</returns>
        [OperationContract(Action = "Update")]
        long Update(CmsDeviceConfigurationData deviceType);

        /// <summary>
        /// Deletes the specified object.
        /// </summary>
        /// <param name="id">Object ID.</param>
        [OperationContract(Action = "Delete")]
        void Delete(long id);

        /// <summary>
        /// Gets an object.
        /// </summary>
        /// <param name="id">Object ID.</param>
        /// <returns>A Device Type Data object (CmsDeviceConfigurationData).</returns>
        [OperationContract(Action = "GetItem")]
        CmsDeviceConfigurationData GetItem(long id);

        /// <summary>
        /// Gets a list of Device Types.
        /// </summary>
        /// <param name="criteria">Device Type Criteria (CmsDeviceConfigurationCriteria).</param>
        /// <returns>Device Type List.</returns>
        [OperationContract(Action = "GetList")]
        List<CmsDeviceConfigurationData> GetList(CmsDeviceConfigurationCriteria criteria);

        /// <summary>
        /// Gets the list.
        /// </summary>
        /// <param name="criteria">The criteria.</param>
        /// <returns>Device Type List.</returns>
        [OperationContract(Action = "GetListInternal", Name = "GetListInternal")]
        List<CmsDeviceConfigurationData> GetListRef(ref CmsDeviceConfigurationCriteria criteria);

        /// <summary>
        /// Reorders the device configurations.
        /// </summary>
        /// <param name="deviceTypes">The device types.</param>
        [OperationContract(Action = "Reorder")]
        void Reorder(List<CmsDeviceConfigurationData> deviceTypes);
        
        /// <summary>
        /// Gets the Device Template.
        /// </summary>
        /// <param name="url">URL.</param>
        /// <param name="deviceModel">Device Model.</param>
        /// <param name="deviceOs">Device Operating System.</param>
        /// <param name="deviceType">Device Type.</param>
        /// <returns>Device Template.</returns>
        [OperationContract(Action = "GetDeviceTemplate")]
        string GetDeviceTemplate(string url, string deviceModel, string deviceOs, string deviceType);
    }
}
