namespace Jallavik.Cms.Device
{
    /// <summary>
    /// The device type properties that can be evaluated or sorted against.
    /// </summary>
    public enum CmsDeviceConfigurationProperty
    {
        /// <summary>
        /// The device type identifier
        /// </summary>
        Id,
        /// <summary>
        /// The device type name
        /// </summary>
        Name,
        /// <summary>
        /// The device type order in which it is matched
        /// </summary>
        Order,
        /// <summary>
        /// The device type minimum width to be matched
        /// </summary>
        Width,
        /// <summary>
        /// The device type minimum height to be matched
        /// </summary>
        Height,
        /// <summary>
        /// The device type list of models to be matched
        /// </summary>
        Models,
        /// <summary>
        /// The device type list of displays usage to be matched
        /// </summary>
        DisplayFor,
        /// <summary>
        /// The device type
        /// </summary>
        DeviceType
    }
}
