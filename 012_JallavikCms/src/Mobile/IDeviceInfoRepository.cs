using System.Collections.Generic;

namespace Jallavik.Cms.Mobile
{

    /// <summary>
    /// Interface for device detection.
    /// </summary>
    public interface IDeviceInfoRepository
    {
        /// <summary>
        /// Gets the device matching the submitted user agent.
        /// </summary>
        /// <param name="userAgent">The user agent.</param>
        /// <returns>The device requested.</returns>
        EkDeviceInfo GetDeviceForRequest(string userAgent);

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
        /// Gets the device by id.
        /// </summary>
        /// <param name="id">The id.</param>
        /// <returns>The device requested.</returns>
        EkDeviceInfo GetDeviceById(string id);

        /// <summary>
        /// Gets the device info by model.
        /// </summary>
        /// <param name="modelName">Name of the model.</param>
        /// <returns>The device requested.</returns>
        List<EkDeviceInfo> GetDeviceInfoByModel(string modelName);
    }
}
