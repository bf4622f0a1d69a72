using System.Collections.Generic;

namespace Jallavik.Cms.UX.Site
{
    /// <summary>
    /// Gives the devices that pages can be previewed in.
    /// </summary>
    public interface IDevicePreviewService
    {
        List<DevicePreview> GetAll();
    }
}
