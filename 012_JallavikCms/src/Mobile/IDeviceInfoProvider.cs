using System.Collections.Generic;

namespace Jallavik.Cms.Mobile
{

    /// <summary>
    /// Interface for device detection.
    /// </summary>
    public interface IDeviceInfoProvider
    {
        /// <summary>
        /// Searches for devices.
        /// </summary>
        /// <param name="searchTerm">The search term.</param>
        /// <returns>A list of matching devices.</returns>
        List<EkDeviceInfo> SearchForDevices(string searchTerm);

        /// <summary>
        /// Gets the available operating systems.
        /// </summary>
        /// <returns>The available operating systems.</returns>
        List<string> GetAvaliableOs();

        /// <summary>
        /// Gets the device information.
        /// </summary>
        /// <param name="userAgent">The user agent.</param>
        /// <returns>Device information.</returns>
        EkDeviceInfo GetDeviceInfo(string userAgent);

        /// <summary>
        /// Gets the device info by model.
        /// </summary>
        /// <param name="modelName">Name of the model.</param>
        /// <returns>The device requested.</returns>
        EkDeviceInfo GetDeviceInfoByModel(string modelName);
    }
}
