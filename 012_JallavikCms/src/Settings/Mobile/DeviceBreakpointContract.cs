namespace Jallavik.Cms.Settings.Mobile
{
    using System;
    using System.ServiceModel;
    using Jallavik.Cms.Common;
    using System.Collections.Generic;

    /// <summary>
    /// Keys for breakpoint criteria. Add members only at the end so existing ordinal values stay
    /// stable.
    /// </summary>
    public enum DeviceBreakpointProperty
    {
        Id,
        Name,
        FileLabel,
        Description,
        Width,
        Height,
        AdaptiveImageData
    }

    /// <summary>
    /// Represents an adaptive image settings object.
    /// </summary>
    [ServiceContract]
    public interface IAdaptiveImageSetting : ICmsObject
    {
        /// <summary>
        /// Returns the adaptive image settings.
        /// </summary>
        [OperationContract]
        AdaptiveImageSettingData GetSettings();

        /// <summary>
        /// Saves the adaptive image settings.
        /// </summary>
        /// <param name="setting">The settings to save.</param>
        [OperationContract]
        void SaveSettings(AdaptiveImageSettingData setting);
    }

    /// <summary>
    /// Represents a DeviceBreakpointManager object.
    /// </summary>
    [ServiceContract(SessionMode = SessionMode.Allowed)]
    [ServiceKnownType(typeof(DeviceBreakpointData))]
    [ServiceKnownType(typeof(DeviceBreakpointCriteria))]
    public interface IDeviceBreakpointManager : ICmsObject
    {
        /// <summary>
        /// Adds new DeviceBreakpointData
        /// </summary>
        /// <param name="deviceBreakpointData">object represents new device breakpoint data</param>
        /// <returns>a DeviceBreakpointData</returns>
        [OperationContract(Action = "Add")]
        DeviceBreakpointData Add(DeviceBreakpointData deviceBreakpointData);

        /// <summary>
        /// Updates an existing DeviceBreakpointData
        /// </summary>
        /// <param name="deviceBreakpointData">object represents DeviceBreakpointData</param>
        /// <returns>a DeviceBreakpointData</returns>
        [OperationContract(Action = "Update")]
        DeviceBreakpointData Update(DeviceBreakpointData deviceBreakpointData);

        /// <summary>
        /// Deletes the specified DeviceBreakpointData
        /// </summary>
        /// <param name="id">DeviceBreakpointData Id</param>
        [OperationContract(Action = "Delete")]
        void Delete(long id);

        /// <summary>
        /// Retrieves DeviceBreakpointData by id
        /// </summary>
        /// <param name="id">DeviceBreakpointData Id</param>
        /// <returns>DeviceBreakpointData</returns>
        [OperationContract(Action = "GetItem")]
        DeviceBreakpointData GetItem(long id);

        /// <summary>
        /// Gets DeviceBreakpointData by the matching criteria
        /// </summary>
        /// <param name="criteria">criteria object.</param>
        /// <returns>List&lt;DeviceBreakpointData&gt;</returns>
        [OperationContract(Action = "GetList")]
        List<DeviceBreakpointData> GetList(DeviceBreakpointCriteria criteria);
    }
}
