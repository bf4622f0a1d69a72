using System;
using System.Collections.Generic;

namespace Jallavik.Cms.Mobile
{
    using Jallavik.Cms.Common;

    /// <summary>
    /// Defines the device preview repository.
    /// </summary>
    public interface IDevicePreviewRepository
    {

        /// <summary>
        /// Adds a <see cref="DevicePreview"/>.
        /// </summary>
        /// <param name="preview">A <see cref="DevicePreview"/>.</param> 
        /// <exception cref="System.ArgumentNullException"></exception>
        /// <exception cref="System.Exception"></exception>
        void AddDevicePreview(DevicePreviewData preview);

        /// <summary>
        /// Updates a <see cref="DevicePreview"/>.
        /// </summary>
        /// <param name="preview">A <see cref="DevicePreview"/>.</param>
        /// <exception cref="System.ArgumentNullException"></exception>
        /// <exception cref="System.Exception"></exception>
        void UpdateDevicePreview(DevicePreviewData preview);

        /// <summary>
        /// Deletes a <see cref="DevicePreview"/>.
        /// </summary>
        /// <param name="id">The <see cref="DevicePreview.Id"/> to delete.</param> 
        /// <exception cref="System.Exception"></exception>
        void DeleteDevicePreview(long id);

        /// <summary>
        /// Updates whether the specified <see cref="DevicePreview.Id"/> is enabled.
        /// </summary>
        /// <param name="id">The <see cref="DevicePreview.Id"/> to update.</param>
        /// <param name="enablePreview">Whether the <see cref="DevicePreview"/> is enabled.</param>
        /// <exception cref="System.ArgumentNullException"></exception>
        /// <exception cref="System.Exception"></exception>
        void UpdateDevicePreview(long id, bool enablePreview);

        /// <summary>
        /// Gets all <see cref="DevicePreviewData"/>.
        /// </summary>
        /// <returns>a <see cref="System.Collections.Generic.List{T}"/> of <see cref="DevicePreviewData"/>.</returns>
        /// <exception cref="System.Exception"></exception>
        List<DevicePreviewData> GetDevicePreviews();

        /// <summary>
        /// Gets a <see cref="DevicePreviewData"/> based off its <paramref name="id"/>.
        /// </summary>
        /// <param name="id">The <see cref="DevicePreviewData.Id"/>.</param>
        /// <returns>The <see cref="DevicePreviewData"/> with <see cref="DevicePreviewData.Id"/> = <paramref name="id"/>.</returns>
        /// <exception cref="System.Exception"></exception>
        DevicePreviewData GetDevicePreview(long id);

        /// <summary>
        /// Gets all <see cref="DevicePreviewData"/> by a <see cref="Jallavik.Cms.Common.Criteria{T}"/>.
        /// </summary>
        /// <param name="criteria">The <see cref="Jallavik.Cms.Common.Criteria{T}"/> to use.</param>
        /// <returns>a <see cref="System.Collections.Generic.List{T}"/> of <see cref="DevicePreviewData"/> from <paramref name="criteria"/>.</returns>
        /// <exception cref="System.Exception"></exception>
        List<DevicePreviewData> GetDevicePreviews(Criteria<DevicePreviewProperty> criteria);

        /// <summary>
        /// Gets a list of all Device Preview Templates.
        /// </summary>
        /// <exception cref="System.Exception"></exception>
        /// <returns>A list of Device Preview Templates.</returns>
        List<DevicePreviewTemplateData> GetDevicePreviewTemplates();
    }
}
