/*
 * Names the device configuration fields, including device type, models and order, for criteria.
 */
using Jallavik.Cms.Common;

namespace Jallavik.Cms.Common
{
    public enum CmsDeviceConfigurationProperty
    {
        Id,
        Name,
        DeviceType,
        DisplayFor,
        Models,
        Order
    }
}
